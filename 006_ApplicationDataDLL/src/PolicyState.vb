' Declares the three policy states, numbered 0, 1 and 2 by default.
Imports System.Xml.Serialization
#Region ""
Public Enum PolicyState
    Disabled
    Enabled
    Scheduled
End Enum
#End Region
