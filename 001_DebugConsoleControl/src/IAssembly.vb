Imports System.Reflection

Namespace IAssembly

    ''' <summary>
    ''' Describes an assembly from its attributes: the entry assembly by default, or the assembly
    ''' that holds a given type.
    ''' </summary>
    Public Class AssemblyInfo

        Private m_Assembly As System.Reflection.Assembly

        ''' <summary>
        ''' The entry assembly; where a host has none, the assembly that asks.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Sub New()
            m_Assembly = System.Reflection.Assembly.GetEntryAssembly()
            ' GetCallingAssembly names the assembly of the method that called New. NoInlining
            ' keeps New as its own stack frame, so inlining cannot move the answer to a caller
            ' further up.
            If m_Assembly Is Nothing Then m_Assembly = System.Reflection.Assembly.GetCallingAssembly()
        End Sub

        Public Sub New(ByVal AssemblyType As System.Type)
            ' AssemblyType must not be Nothing; reading .Assembly from Nothing throws a
            ' NullReferenceException.
            m_Assembly = AssemblyType.Assembly
        End Sub

        Public ReadOnly Property Assembly_Title() As String
            Get
                Dim attribute As AssemblyTitleAttribute = m_Assembly.GetCustomAttribute(Of AssemblyTitleAttribute)()
                ' A missing attribute and an empty title both fall back to the simple assembly
                ' name. For example, a Tool.dll with no AssemblyTitle gives "Tool".
                If attribute Is Nothing OrElse attribute.Title = "" Then Return m_Assembly.GetName().Name
                Return attribute.Title
            End Get
        End Property

        Public ReadOnly Property Assembly_Version() As Version
            Get
                ' This is the AssemblyVersion held in the assembly's name, not the file version.
                Return m_Assembly.GetName().Version
            End Get
        End Property

        Public ReadOnly Property Assembly_Configuration() As String
            Get
                Dim attribute As AssemblyConfigurationAttribute = m_Assembly.GetCustomAttribute(Of AssemblyConfigurationAttribute)()
                ' Without the attribute this returns "" rather than Nothing. Unlike the title, an
                ' empty Configuration is returned as it is.
                If attribute Is Nothing Then Return ""
                Return attribute.Configuration
            End Get
        End Property

        Public ReadOnly Property Assembly_Location() As String
            Get
                ' Location can be "" for an assembly loaded from bytes rather than from a file.
                Return m_Assembly.Location
            End Get
        End Property

    End Class

End Namespace
