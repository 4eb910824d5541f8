' Stand-in for the CAD host's add-in tools (SolidWorksTools): the attribute that gives the
' registration its title, description and start-up choice.
Namespace SolidWorksTools

    <AttributeUsage(AttributeTargets.Class)>
    Public Class SwAddinAttribute
        Inherits Attribute

        Public Property Description As String
        Public Property Title As String
        Public Property LoadAtStartup As Boolean
    End Class

End Namespace
