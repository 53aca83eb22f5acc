Namespace Launcher
Module AssemblyInfo
    ''' <summary>
    ''' Same "TokenEvaluator" prefix as the class names written to the log.
    ''' </summary>
    Public Const ASSEMBLY_NAME As String = "TokenEvaluator"
End Module
End Namespace
