Option Strict On
Option Explicit On 

''' <summary>
''' This form has no controls, and Main never opens it.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

End Class
