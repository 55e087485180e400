Imports System.ComponentModel
Imports System.Configuration.Install

''' <summary>
''' Installs the service under LocalSystem with automatic start.
''' </summary>
Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
