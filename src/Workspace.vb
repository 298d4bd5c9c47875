' Shared helpers around the raster workspace factory. They open a folder as a workspace or as an
' IRasterWorkspace2, check whether a named raster dataset exists in a folder, and check a
' workspace name against an allowed character set. The three folder methods give Nothing or False
' when the folder does not exist. They release the factory in Finally and log errors to Logfile
' before rethrowing. A returned workspace is not released here, so it belongs to the caller.
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Geodatabase

Public Class Workspace

    Public Enum WorkspaceType
        Kein
        Raster
        Shape
    End Enum

    Public Shared Function OpenWorkspace(vWorkspaceFullPath As String, vWorkspaceType As WorkspaceType) As IWorkspace

        Dim pWorkspaceFactory As IWorkspaceFactory = Nothing
        Dim pWorkspace As IWorkspace = Nothing
        Try
            If Not System.IO.Directory.Exists(vWorkspaceFullPath) Then
                Return Nothing
            End If

            ' Only Raster creates a factory; Shape and Kein leave it Nothing, so those types
            ' return Nothing.
            Select Case vWorkspaceType
                Case WorkspaceType.Raster
                    pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesRaster.RasterWorkspaceFactory
                Case WorkspaceType.Shape
            End Select

            If pWorkspaceFactory IsNot Nothing Then
                pWorkspace = pWorkspaceFactory.OpenFromFile(vWorkspaceFullPath, 0)
            End If

            Return pWorkspace
        Catch ex As Exception
            Logfile.toFile("Error in OpenWorkspace: vWorkspaceFullPath: " & vWorkspaceFullPath & " ErrorMessage: ", ex)
            Throw ex
        Finally
            ComReleaser.ReleaseCOMObject(pWorkspaceFactory) : pWorkspaceFactory = Nothing
            ' Only the local is cleared, not released, because the same object is handed back to
            ' the caller.
            pWorkspace = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Raster als IRasterWorkspace2 öffnen
    ''' </summary>
    Public Shared Function OpenRasterWorkspace2(vWorkspaceFullPath As String) As IRasterWorkspace2

        Dim pWorkspaceFactory As IWorkspaceFactory = Nothing
        Dim pWorkspace As IWorkspace = Nothing
        Try
            If Not System.IO.Directory.Exists(vWorkspaceFullPath) Then
                Return Nothing
            End If

            pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesRaster.RasterWorkspaceFactory

            If pWorkspaceFactory IsNot Nothing Then
                pWorkspace = pWorkspaceFactory.OpenFromFile(vWorkspaceFullPath, 0)
            End If
            ' The opened raster workspace is cast to IRasterWorkspace2 for the caller.
            Return CType(pWorkspace, IRasterWorkspace2)

        Catch ex As Exception
            Logfile.toFile("Error in OpenRasterWorkspace2: vWorkspaceFullPath: " & vWorkspaceFullPath & " ErrorMessage", ex)
            Throw ex
        Finally
            ComReleaser.ReleaseCOMObject(pWorkspaceFactory) : pWorkspaceFactory = Nothing
            pWorkspace = Nothing
        End Try
    End Function

    Public Shared Function RasterExists(vWorkspaceFullPath As String, vRasterName As String) As Boolean
        Dim pWorkspaceFactory As IWorkspaceFactory = Nothing
        Dim pWorkspace As IWorkspace = Nothing
        Dim pDatasetNameEnum As IEnumDatasetName = Nothing
        Dim pDatasetName As IDatasetName = Nothing
        Dim pDatasetType As esriDatasetType = Nothing
        Try
            If Not System.IO.Directory.Exists(vWorkspaceFullPath) Then
                Return False
            End If
            pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesRaster.RasterWorkspaceFactory

            pWorkspace = pWorkspaceFactory.OpenFromFile(vWorkspaceFullPath, 0)
            ' The factory and the workspace are released as soon as the next object has been
            ' obtained from them. The Finally block covers the paths where an exception stops this
            ' earlier.
            ComReleaser.ReleaseCOMObject(pWorkspaceFactory)

            ' Only raster dataset names are requested, and the Type check inside the loop filters
            ' on the same type.
            pDatasetNameEnum = pWorkspace.DatasetNames(esriDatasetType.esriDTRasterDataset)
            ComReleaser.ReleaseCOMObject(pWorkspace)

            pDatasetName = pDatasetNameEnum.Next
            Do Until pDatasetName Is Nothing
                pDatasetType = pDatasetName.Type
                If pDatasetType = esriDatasetType.esriDTRasterDataset Then
                    ' Both names are lowercased, so "DEM" matches "dem". The first match returns
                    ' True, and Finally releases whatever is still held.
                    If pDatasetName.Name.ToLower = vRasterName.ToLower Then
                        Return True
                    End If
                End If
                ComReleaser.ReleaseCOMObject(pDatasetType) : pDatasetType = Nothing
                ComReleaser.ReleaseCOMObject(pDatasetName) : pDatasetName = Nothing
                pDatasetName = pDatasetNameEnum.Next
            Loop

            ' Reached when the enumerator returns Nothing without a match.
            Return False

        Catch ex As Exception
            Logfile.toFile("Error in RasterExists: WorkspaceName: " & vWorkspaceFullPath & " RasterName: " & vRasterName & " ErrorMessage", ex)
            Throw ex
        Finally
            ComReleaser.ReleaseCOMObject(pDatasetType) : pDatasetType = Nothing
            ComReleaser.ReleaseCOMObject(pDatasetName) : pDatasetName = Nothing
            ComReleaser.ReleaseCOMObject(pDatasetNameEnum) : pDatasetNameEnum = Nothing
            ComReleaser.ReleaseCOMObject(pWorkspace) : pWorkspace = Nothing
            ComReleaser.ReleaseCOMObject(pWorkspaceFactory) : pWorkspaceFactory = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rueckgabewert für CheckWorkspaceName()
    ''' </summary>
    Public Enum CheckWorkspaceNameResult
        OK
        ContainsSpaces
        ContainsSpecialCharacters
        StartsWithNumber
        ContainsSpacesAndSpecialCharacters
        EmptyString
    End Enum

    ''' <summary>
    ''' Workspace-Namen auf zulässige Zeichen prüfen
    ''' </summary>
    Public Shared Function CheckWorkspaceName(vWorkspaceName As String) As CheckWorkspaceNameResult
        ' Keeps its default OK and becomes ContainsSpaces only when a space is found.
        Dim vContainsSpaces As CheckWorkspaceNameResult
        Try
            ' The checks run in order: empty, then leading digit, then spaces, then the character
            ' loop. A name starting with a digit therefore reports StartsWithNumber even if it
            ' also has spaces or other characters.
            If vWorkspaceName.Length = 0 Then Return CheckWorkspaceNameResult.EmptyString
            If Char.IsNumber(vWorkspaceName(0)) Then Return CheckWorkspaceNameResult.StartsWithNumber
            If vWorkspaceName.Contains(" ") Then vContainsSpaces = CheckWorkspaceNameResult.ContainsSpaces

            ' vWorkspaceNameZulaessig hier initialisieren,
            ' weil __wenige__ Zeichen zulässig sind.
            Dim vWorkspaceNameZulaessig As New List(Of Char)
            ' The allowed set is the 26 lowercase Latin letters plus underscore; digits and the
            ' space are accepted separately in the loop below.
            vWorkspaceNameZulaessig.Add("q"c) : vWorkspaceNameZulaessig.Add("w"c)
            vWorkspaceNameZulaessig.Add("e"c) : vWorkspaceNameZulaessig.Add("r"c)
            vWorkspaceNameZulaessig.Add("t"c) : vWorkspaceNameZulaessig.Add("z"c)
            vWorkspaceNameZulaessig.Add("u"c) : vWorkspaceNameZulaessig.Add("i"c)
            vWorkspaceNameZulaessig.Add("o"c) : vWorkspaceNameZulaessig.Add("p"c)
            vWorkspaceNameZulaessig.Add("a"c) : vWorkspaceNameZulaessig.Add("s"c)
            vWorkspaceNameZulaessig.Add("d"c) : vWorkspaceNameZulaessig.Add("f"c)
            vWorkspaceNameZulaessig.Add("g"c) : vWorkspaceNameZulaessig.Add("h"c)
            vWorkspaceNameZulaessig.Add("j"c) : vWorkspaceNameZulaessig.Add("k"c)
            vWorkspaceNameZulaessig.Add("l"c) : vWorkspaceNameZulaessig.Add("y"c)
            vWorkspaceNameZulaessig.Add("x"c) : vWorkspaceNameZulaessig.Add("c"c)
            vWorkspaceNameZulaessig.Add("v"c) : vWorkspaceNameZulaessig.Add("b"c)
            vWorkspaceNameZulaessig.Add("n"c) : vWorkspaceNameZulaessig.Add("m"c)
            vWorkspaceNameZulaessig.Add("_"c)
            ' Lowercasing lets uppercase letters pass, and the first character outside the set
            ' ends the check. Examples: "my data-1" gives ContainsSpacesAndSpecialCharacters, "my
            ' data" gives ContainsSpaces, and "Höhe" gives ContainsSpecialCharacters because ö is
            ' not listed. Char.IsNumber accepts any Unicode numeric character, not only 0 to 9.
            For Each vChar As Char In vWorkspaceName.ToLower
                If (Char.IsNumber(vChar) Or vWorkspaceNameZulaessig.Contains(vChar) Or vChar = " "c) = False Then
                    If vContainsSpaces = CheckWorkspaceNameResult.ContainsSpaces Then
                        Return CheckWorkspaceNameResult.ContainsSpacesAndSpecialCharacters
                    Else
                        Return CheckWorkspaceNameResult.ContainsSpecialCharacters
                    End If
                End If
            Next
            If vContainsSpaces = CheckWorkspaceNameResult.ContainsSpaces Then Return vContainsSpaces
            Return CheckWorkspaceNameResult.OK

        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
