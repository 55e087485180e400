''' <summary>Which contacts a contact list shows: all, individuals only or groups only.</summary>
Public Enum ContactRecipientOpt
    All = 0
    IndividualsOnly = 1
    GroupsOnly = 2
End Enum
