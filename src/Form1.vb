''' <summary>
''' Form whose constructor runs the base constructor, then InitializeComponent.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

End Class
