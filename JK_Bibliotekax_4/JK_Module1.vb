Public Module JK_Module1
    ''' <summary>The settings the program registers (the configuration dialog lists them).</summary>
    Public MyApp_Par_Dodatkowe As New JK_Struktury.MyApp_Par_Dodatkowe_Class

    ''' <summary>Where JK_obsluga_bledow reports an error: the status log, a message, the status bar.</summary>
    Public _Bledy_Do_Logu As Boolean
    Public _Bledy_Do_Komunikatu As Boolean
    Public _Bledy_Do_Statusu As Boolean
End Module
