Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports NUnit.Framework
Imports RTM6

''' <summary>
''' A form as the applications build them for InternalForm.NewForm: it is its own MyParent, holds
''' the bound-field collections, and takes the events of its fields in public members
''' FIELD_EVENT.
''' </summary>
Public Class RuntimeTestForm
    Inherits Form
    Public MyParent As Object
    Public MyFillCollection As New Collection
    Public MyFillNameCollection As New Collection
    Public SRV_STRINGRECEIVED As Object
    Public CLI_CONNECT As Object
    Public CLI_DATARECEIVED As Object

    Public Sub New(ByVal nome As String)
        MyParent = Me
        Name = nome
    End Sub

    ''' <summary>
    ''' Writes the .frm text to a temporary file and builds this form from it with the runtime's
    ''' form processor.
    ''' </summary>
    Public Sub Build(ByVal frm As String)
        Dim percorso As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".frm")
        File.WriteAllText(percorso, frm)
        ModGlobals.InternalFormProcessor.NewForm(percorso, Me)
    End Sub

    ''' <summary>
    ''' Lets the form's events run until the condition holds or five seconds pass.
    ''' </summary>
    Public Function WaitFor(ByVal condizione As Func(Of Boolean)) As Boolean
        Dim fine As Date = Now.AddSeconds(5)
        While Not condizione() AndAlso Now < fine
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return condizione()
    End Function
End Class

''' <summary>
''' A record as the applications declare them: properties listed in __Fields.
''' </summary>
Public Class RuntimeTestRecord
    Public __Fields As String = "Codice|Nome"
    Public Property Codice As String
    Public Property Nome As String
End Class

<TestFixture>
Public Class RuntimeTests
    <SetUp>
    Public Sub Start()
        TestDb.StartRuntime()
    End Sub

    <Test>
    Public Sub NewFormPlacesEachFieldAtItsSlot()
        Using f As New RuntimeTestForm("Prova")
            f.Build("FIELD NOME TYPE TEXTBOX ;" & vbLf &
                    "FIELD CONFERMA TYPE BUTTON & TEXT ""Ok"" ;" & vbLf &
                    "SCREEN ""Anagrafica"" {" & vbLf &
                    "Nome: [NOME      ]" & vbLf &
                    vbLf &
                    "   Salva [CONFERMA ]" & vbLf &
                    "}" & vbLf)
            Dim nome As Control = ModGlobals.FindControl(f, "Container_NOME")
            Dim conferma As Control = ModGlobals.FindControl(f, "Container_CONFERMA")
            Assert.AreEqual("Anagrafica", f.Text)
            Assert.AreEqual(New Rectangle(6 * 10 + 5, 0, 12 * 10, 25), nome.Bounds)
            Assert.AreEqual(New Point(9 * 10 + 5, 2 * 25), conferma.Location)
        End Using
    End Sub

    <Test>
    Public Sub EvalComputesAFormulaWithAnAddedVariable()
        Dim r As ClsReflection = ModGlobals.InternalReflection
        Assert.IsTrue(r.AddVariable("prezzo", 12.5))
        Assert.AreEqual(27.5, r.Eval("prezzo * 2 + 2.5"))
        r.RemoveVariable("prezzo")
    End Sub

    <Test>
    Public Sub LetValueRecordCopiesFieldsMatchedIgnoringCase()
        Dim r As ClsReflection = ModGlobals.InternalReflection
        Dim origine As New RuntimeTestRecord With {.Codice = "A1", .Nome = "Anna"}
        origine.__Fields = "CODICE|nome"
        Dim destinazione As New RuntimeTestRecord
        r.Let_Value_Record(destinazione, origine)
        Assert.AreEqual({"A1", "Anna"}, {destinazione.Codice, destinazione.Nome})
        Assert.IsTrue(r.HasProperty(destinazione, "__Fields"))
    End Sub

    <Test>
    Public Sub TcpServerAndClientFieldsPassAString()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim porta As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Using f As New RuntimeTestForm("Rete")
            f.Build("FIELD SRV TYPE SERVER & PORT " & porta & " & AUTORUN ;" & vbLf &
                    "FIELD CLI TYPE CLIENT & IPADDRESS 127.0.0.1 & PORT " & porta & " & AUTORUN ;" & vbLf &
                    "SCREEN ""Rete"" {" & vbLf & "[SRV] [CLI]" & vbLf & "}" & vbLf)
            f.Show()
            Assert.IsTrue(f.WaitFor(Function() f.CLI_CONNECT IsNot Nothing))
            CType(ModGlobals.FindControl(f, "CLI"), TCPControl).Client.SendString(7, "ciao")
            Assert.IsTrue(f.WaitFor(Function() f.SRV_STRINGRECEIVED IsNot Nothing))
            Assert.AreEqual({7, "ciao"}, {f.SRV_STRINGRECEIVED(1), f.SRV_STRINGRECEIVED(2)})
            ' A file sent by the server into the client's folder dalserver\ is written there.
            Dim documento As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".txt")
            File.WriteAllText(documento, "dal server")
            Directory.CreateDirectory("dalserver")
            CType(f.SRV_STRINGRECEIVED(0), tcpConnection).SendFile(8, documento, "dalserver\")
            Assert.IsTrue(f.WaitFor(Function() f.CLI_DATARECEIVED IsNot Nothing))
            Assert.AreEqual("dal server", File.ReadAllText(Path.Combine("dalserver", Path.GetFileName(documento))))
        End Using
    End Sub
End Class
