' Declares the Settings class with no fields or members.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Web

Public Class Settings

End Class
