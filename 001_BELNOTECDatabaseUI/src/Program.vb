''' <summary>
''' Start of the program: the management window in separate-app mode.
''' </summary>
Module Program

  Sub Main()
    Application.EnableVisualStyles()
    Application.SetCompatibleTextRenderingDefault(False)
    Call New DatabaseManagement().ManageDatabase(True, Nothing)
  End Sub

End Module
