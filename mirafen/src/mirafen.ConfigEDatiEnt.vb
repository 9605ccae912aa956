Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Configuration
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Aec.ApplicationServices
Imports Autodesk
Imports System.IO
Imports Microsoft.VisualBasic

Partial Public Class mirafen
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication


    ''' <summary>
    ''' Reads the setting from mirafen.dll.config in the add-in's own folder, not from the host
    ''' application's configuration file.
    ''' </summary>
    Public Function leggeConfig(ByVal param As String) As String

        Dim risposta As String = ""

        Try
            ' Risalgo al percorso la dll
            Dim percorsoDll As String = System.Reflection.Assembly.GetExecutingAssembly().Location
            ' estrapolo il percorso della dll dal percorso del file
            Dim percorsoCartella As String = Path.GetDirectoryName(percorsoDll)

            ' Ottengo la configurazione per il file di configurazione
            Dim mappaConfigFile As ExeConfigurationFileMap = New ExeConfigurationFileMap With {
                    .ExeConfigFilename = percorsoCartella & "\mirafen.dll.config"
                }
            ' leggo la configurazione
            Dim config As Configuration = ConfigurationManager.OpenMappedExeConfiguration(mappaConfigFile, ConfigurationUserLevel.None)

            ' A missing key makes Item return Nothing, so reading Value throws and the empty catch
            ' below swallows it.
            risposta = config.AppSettings.Settings.Item(param).Value

        Catch ex As Exception

        End Try

        ' Any failure returns "", so callers cannot tell a missing setting from an empty value.
        Return risposta

    End Function

    Public Class datiTabella
        Public Property ent As String
        Public Property tipo As String
        Public Property val As String
        Public Property rango As String
    End Class

    ''' <summary>
    ''' The three dictionaries start as Nothing and must be assigned before entries are added.
    ''' </summary>
    Public Class datiEnt
        Public Property id As UInteger
        Public Property pos As String
        Public Property tipo As String
        Public Property progressive As Dictionary(Of String, String)
        Public Property editabili As Dictionary(Of String, String)
        Public Property verifiche As Dictionary(Of String, List(Of String))
    End Class

End Class
