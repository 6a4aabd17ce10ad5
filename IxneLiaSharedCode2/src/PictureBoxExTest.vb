Imports NUnit.Framework

<TestFixture()> _
Public Class PictureBoxExTest

    <Test()> _
    Public Sub PaintsIconAtTopLeft()
        Dim box As New PictureBoxEx
        box.Size = New Size(64, 64)
        box.BackColor = Color.White
        Dim iconBitmap As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(iconBitmap)
            g.Clear(Color.Red)
        End Using
        ' The icon is a solid red 16 by 16 square.
        box.Icon = Icon.FromHandle(iconBitmap.GetHicon())
        Dim drawn As New Bitmap(64, 64)
        box.DrawToBitmap(drawn, New Rectangle(0, 0, 64, 64))
        ' Pixel (2, 2) falls inside the icon drawn at the top-left corner, so it is red. Pixel
        ' (40, 40) lies outside the icon, where the white background shows.
        Assert.AreEqual(Color.Red.ToArgb(), drawn.GetPixel(2, 2).ToArgb())
        Assert.AreNotEqual(Color.Red.ToArgb(), drawn.GetPixel(40, 40).ToArgb())
    End Sub
End Class
