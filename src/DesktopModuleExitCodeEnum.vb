''' <summary>
''' Exit codes of DesktopModule.Main that the dialogs test for.
''' </summary>
Public Enum DesktopModuleExitCodeEnum
    FINISHED_OK = 0
    EXIT_NOT_SPLIT = 2
    EXIT_NOT_LICENSED = 5
    EXIT_SEARCH_TEXT_NOT_FOUND = 318
End Enum
