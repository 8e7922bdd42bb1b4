Namespace My
    Partial Friend Class MyApplication
        ' Info describes this plug-in's assembly (its folder holds settings.xml and the icons), not
        ' the program that loaded it.
        Friend Shadows ReadOnly Property Info As New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(MyApplication).Assembly)
    End Class
End Namespace
