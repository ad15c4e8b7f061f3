Imports System.IO
Imports NUnit.Framework

<TestFixture>
Public Class INIPlugInTests
    <Test>
    Public Sub ReadINIThenGetINIOfPresentAndMissingKeys()
        ' A unique temp file name per run.
        Dim f As String = Path.Combine(Path.GetTempPath(), "initest_" & Guid.NewGuid().ToString("N") & ".ini")
        ' A comment line, two sections, spaces around "=", and a value that holds a second "=".
        File.WriteAllText(f, "; comment" & vbCrLf & "[PATH]" & vbCrLf & "FILEIN = C:\in" & vbCrLf & "[GENERAL]" & vbCrLf & "Formula = a = b" & vbCrLf)
        Try
            Dim ini As New INIPlugIn.IINIPlugIn
            Assert.IsTrue(ini.ReadINI(f))
            ' Section and key match despite different case.
            Assert.AreEqual("C:\in", ini.getINI("path", "filein"))
            ' The spaces are gone from the returned value.
            Assert.AreEqual("a=b", ini.getINI("GENERAL", "Formula"))
            Assert.AreEqual(ini.NOTFOUND, ini.getINI("PATH", "MISSING"))
        Finally
            ' The file is deleted even when an assert fails.
            File.Delete(f)
        End Try
    End Sub
End Class
