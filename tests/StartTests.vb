''' <summary>
''' Checks that startup shows the sample grids fitted at 538 / 2000.
''' </summary>
Public Class StartTests
    <Fact>
    Sub StartShowsTheSampleFittedToTheDrawing()
        Using f = Start()
            Assert.Equal({3, 2, 1, 2, 1}, Counts(f))
            Assert.Equal(538.0 / 2000, Field(f, "scaleFactor"), 4)
        End Using
    End Sub
End Class
