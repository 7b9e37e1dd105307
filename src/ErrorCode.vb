''' <summary>
''' Error code constants; NotFoundFolder, declared without modifier, is private here.
''' </summary>
Module ErrorCode

    Const NotFoundFolder As Integer = &H1

End Module
