Imports System.ComponentModel
Imports System.Configuration.Install

''' <summary>
''' Installs as LocalSystem and starts automatically.
''' </summary>
Public Class ProjectInstaller

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

End Class
