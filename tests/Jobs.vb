''' <summary>One short test for each job of shared/JOBS.md, through FormMain as the program runs it.</summary>
Public Class Jobs
    ''' <summary>Paints the field as picScreen's Paint handler does, over the field image.</summary>
    Private Function PaintScreen() As Bitmap
        Dim Screen As PictureBox = Part("picScreen")
        PaintScreen = New Bitmap(Screen.Image)
        Using G As Graphics = Graphics.FromImage(PaintScreen)
            CallForm("picScreen_Paint", Screen, New PaintEventArgs(G, Screen.ClientRectangle))
        End Using
    End Function

    <Fact>
    Public Sub Job01_Start_ShowsTheTitleWithAnEmptyRanking()
        OnUi(Sub()
                 Dim F As FormMain = Main()
                 ToTitle()
                 Assert.Equal(New Size(639, 639), DirectCast(Part("picScreen"), PictureBox).ClientSize)
                 Assert.Equal(FormBorderStyle.None, F.FormBorderStyle)
                 Dim Shot As Bitmap = PaintScreen()
                 Assert.Equal(Color.Gold.ToArgb, Shot.GetPixel(160, 165).ToArgb)
                 Assert.Equal(5, DirectCast(Field("Ranking"), IList).Count)
             End Sub)
    End Sub
End Class
