'Stand-in for Microsoft's Exception Management Application Block (Microsoft.ApplicationBlocks.ExceptionManagement),
'which no registry serves: Publish writes the exception to standard error.
Namespace Microsoft.ApplicationBlocks.ExceptionManagement
    Public NotInheritable Class ExceptionManager
        Public Shared Sub Publish(ByVal exception As Exception)
            Console.Error.WriteLine("{0}: {1}{2}{3}", exception.GetType().FullName, exception.Message, Environment.NewLine, exception.StackTrace)
        End Sub
    End Class
End Namespace
