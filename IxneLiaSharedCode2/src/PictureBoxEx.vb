Option Strict On
Option Explicit On

''' <summary>
''' When Icon is set, only the icon is painted at the top-left corner, in place of the normal
''' picture box drawing.
''' </summary>
Public Class PictureBoxEx

    Private mIcon As System.Drawing.Icon

    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub 'New

    ' Define the Icon property.
    Public Property Icon As Icon
        Get
            Return mIcon
        End Get

        Set(ByVal value As Icon)
            mIcon = value
        End Set
    End Property

    ' The OnPaint method draws the Icon if it is defined. 
    ' Otherwise, it calls the base class's OnPaint method.
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)

        If mIcon Is Nothing Then
            MyBase.OnPaint(pe)
        Else
            ' Base OnPaint is skipped here, so neither Image nor Paint event handlers are drawn
            ' while an icon is set.
            pe.Graphics.DrawIcon(mIcon, 0, 0)
        End If
    End Sub

End Class
