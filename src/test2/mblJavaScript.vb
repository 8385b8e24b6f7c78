Namespace test2
Module mblJavaScript

    ''' <summary>
    ''' Calling foo has no effect because its body holds no statements.
    ''' </summary>
    Sub foo()

    End Sub

End Module
End Namespace
