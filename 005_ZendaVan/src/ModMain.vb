''' <summary>
''' What the forms share: the phrase table frmMain loads at start and the edition flag.
''' </summary>
Module ModMain

    ''' <summary>
    ''' Set by frmMain's Load; every form and the installation queue translate through it.
    ''' </summary>
    Public LanguageResource As clsLanguageResources

    ''' <summary>
    ''' The corporate edition gives the main window its darker style.
    ''' </summary>
    Public gbl_IsCorporateVersion As Boolean = False

End Module
