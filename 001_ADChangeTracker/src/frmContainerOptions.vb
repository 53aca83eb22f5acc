' Form whose constructor just runs the base and designer setup.
Option Strict Off
Option Explicit On

Public Class frmContainerOptions

    Public Sub New()

        MyBase.New()

        Me.InitializeComponent()

    End Sub

End Class
