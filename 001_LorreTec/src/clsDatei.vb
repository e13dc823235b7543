' Checks for, creates and deletes the file TPG0001.bew in the directory held in
' clsKassenverzeichnis.aktKassenverzeichnis, and appends error lines to a per-machine log file.
' That shared path must be set before Datei_erzeugen or Datei_loeschen run. Datei_erzeugen calls
' Datei_vorhanden first and writes the file, with one text line, only when it is absent; otherwise
' it shows a dialog. The check, create and delete methods catch their own exceptions and show a
' frmMessagebox dialog, so callers get no error back.
Option Strict Off
Option Explicit On
Imports System.IO
Public Class clsDatei

    Dim clsDateipfad As New clsKassenverzeichnis
    Function Datei_vorhanden(ByVal Datei As String) As Boolean

        Try

            ' File.Exists returns False instead of throwing for a missing, invalid or inaccessible
            ' path, so the catch below is seldom reached; when it is, the function returns its
            ' default, False.
            If System.IO.File.Exists(Datei) = True Then
                Datei_vorhanden = True
            Else
                Datei_vorhanden = False
            End If

        Catch ex As Exception

            Dim frmMessagebox5 As New frmMessagebox("Es ist ein Fehler aufgetreten!", "Datei", 2, 1)
            frmMessagebox5.ShowDialog()

        End Try

    End Function

    ''' <summary>
    ''' Gets the folder of the running assembly by wrapping Assembly.Location in a FileInfo and
    ''' returning its DirectoryName.
    ''' </summary>
    Private Function GetAppDLLPath_alt() As String


        Dim s As String
        Dim fiAssem As System.IO.FileInfo

        s = System.Reflection.Assembly.GetExecutingAssembly().Location
        fiAssem = New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)

        Return fiAssem.DirectoryName()

    End Function

    ''' <summary>
    ''' Shared, so it can be called without an instance; opens the log in append mode, creating the
    ''' file if needed, and does not catch exceptions, so a missing c:\mfserver folder throws to the
    ''' caller.
    ''' </summary>
    Public Shared Sub WriteLogFile(ByVal message As String)

        Dim writer As New System.IO.StreamWriter("c:\mfserver\TischplanError-" + System.Environment.MachineName + ".Log", True)
        writer.WriteLine("Fehler: " + System.DateTime.Now.ToLongTimeString() + " " + System.DateTime.Now.Millisecond.ToString() + "   " + message)
        writer.Close()

    End Sub
    Sub Datei_erzeugen()


        'Datei im Kassenverzeichnis erzeugen.
        Dim f As System.IO.FileStream
        Dim sw As StreamWriter

        Dim strDatei As String
        Dim Bewegungsdatei As String
        Bewegungsdatei = "TPG0001.bew"

        ' VB's & treats a Nothing path as an empty string, so an unset aktKassenverzeichnis gives
        ' "\TPG0001.bew" at the current drive's root.
        strDatei = clsKassenverzeichnis.aktKassenverzeichnis & "\" & Bewegungsdatei

        If Datei_vorhanden(strDatei) = False Then

            Try

                ' CreateNew throws if the file appeared after the existence check; that exception
                ' lands in the dialog below.
                f = New FileStream(strDatei, FileMode.CreateNew)
                sw = New StreamWriter(f)
                sw.WriteLine("Tischplan gesperrt!")
                sw.Close()
                f.Close()

            Catch ex As Exception

                Dim frmMessagebox5 As New frmMessagebox("Es ist ein Fehler aufgetreten!", "Datei", 2, 1)
                frmMessagebox5.ShowDialog()

            End Try


        Else
            Dim frmMessagebox6 As New frmMessagebox("Datei exisitiert bereits!", "Datei", 2, 1)
            frmMessagebox6.ShowDialog()
        End If


    End Sub
    Sub Datei_loeschen()


        'Datei im Kassenverzeichnis löschen.
        Dim Dateiname, DateinameSP As String
        Dim Bewegungsdatei As String

        Bewegungsdatei = "TPG0001.bew"



        Dateiname = clsKassenverzeichnis.aktKassenverzeichnis & "\" & Bewegungsdatei


        Try

            'Vorhandene Bewegungsdatei löschen.
            If System.IO.File.Exists(Dateiname) = True Then

                System.IO.File.Delete(Dateiname)

            End If

        Catch ex As Exception

            Dim frmMessagebox2 As New frmMessagebox("Es ist ein Fehler aufgetreten!", "Datei", 2, 1)
            frmMessagebox2.ShowDialog()

        End Try

    End Sub
End Class
