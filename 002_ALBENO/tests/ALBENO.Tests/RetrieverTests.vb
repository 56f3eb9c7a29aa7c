Imports System.IO
Imports Xunit

''' <summary>
''' The Argos Retriever entry of the File menu, shown when the registry names the Retriever's project
''' folder: the registry stand-in reads the file that WINAPI_REGISTRY names.
''' </summary>
Public Class RetrieverTests
    <Fact>
    Public Sub TheRetrieverEntryAppearsWhenTheRegistryNamesItsProjectFolder()
        Dim project As String = AlbenoRun.NewFolder()
        Dim registry As String = Path.Combine(project, "registry.reg")
        File.WriteAllLines(registry, {"REGEDIT4", "", "[HKEY_LOCAL_MACHINE\SOFTWARE\SyneNia\ArgosFetch]", "@=""" & project.Replace("\", "\\") & """"})
        Environment.SetEnvironmentVariable("WINAPI_REGISTRY", registry)
        Try
            Using gpe As New GpeSession()
                Assert.Equal(project, ALBENO.modPublic.RetrieverProject)
                Assert.True(gpe.Form.mnuLoadDAPretriever.Available)
            End Using
        Finally
            Environment.SetEnvironmentVariable("WINAPI_REGISTRY", Nothing)
        End Try
    End Sub
End Class
