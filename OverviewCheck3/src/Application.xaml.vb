Class Application

    Friend ReadOnly Property Info As ApplicationServices.AssemblyInfo
        <DebuggerHidden>
        Get
            ' A new AssemblyInfo for the executing assembly is built on every read.
            Return New ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
