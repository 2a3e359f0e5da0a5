''' <summary>
''' Exposes metadata of the assembly containing this code, building a new AssemblyInfo on every
''' read.
''' </summary>
Class Application

    Friend ReadOnly Property Info As ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
