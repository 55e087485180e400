' Stand-in for the DevExpress data event arguments (namespace DevExpress.Web.Data) that the grid
' raises for its row commands.
Imports System.ComponentModel

Namespace DevExpress.Web.Data

    Public Class ASPxDataDeletingEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal inKeys As OrderedDictionary, ByVal inValues As OrderedDictionary)
            Keys = inKeys
            Values = inValues
        End Sub

        Public ReadOnly Property Keys As OrderedDictionary
        Public ReadOnly Property Values As OrderedDictionary
    End Class

    Public Class ASPxDataInsertingEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal inNewValues As OrderedDictionary)
            NewValues = inNewValues
        End Sub

        Public ReadOnly Property NewValues As OrderedDictionary
    End Class

    Public Class ASPxDataUpdatingEventArgs
        Inherits ASPxDataInsertingEventArgs

        Public Sub New(ByVal inKeys As OrderedDictionary, ByVal inOldValues As OrderedDictionary, ByVal inNewValues As OrderedDictionary)
            MyBase.New(inNewValues)
            Keys = inKeys
            OldValues = inOldValues
        End Sub

        Public ReadOnly Property Keys As OrderedDictionary
        Public ReadOnly Property OldValues As OrderedDictionary
    End Class

    Public Class ASPxStartRowEditingEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal inEditingKeyValue As Object)
            EditingKeyValue = inEditingKeyValue
        End Sub

        Public ReadOnly Property EditingKeyValue As Object
    End Class

End Namespace
