Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers from a timer the windows that a job opens modally, as a person would: keeps the text of
''' each message box and closes it, and hands another window to the action given for its type, once.
''' </summary>
Friend Class Janelas
    Implements IDisposable

    Public Shared ReadOnly CaminhoApp As String = Application.StartupPath & "\"
    Public ReadOnly Mensagens As New List(Of String)
    Private ReadOnly acoes As New List(Of KeyValuePair(Of String, Action(Of Form)))
    Private ReadOnly respondidas As New HashSet(Of Form)
    Private WithEvents relogio As New Timer With {.Interval = 50}

    Public Sub New()
        relogio.Start()
    End Sub

    Public Sub Quando(ByVal Tipo As String, ByVal Acao As Action(Of Form))
        acoes.Add(New KeyValuePair(Of String, Action(Of Form))(Tipo, Acao))
    End Sub

    Private Sub relogio_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles relogio.Tick
        For Each janela As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not janela.Visible OrElse respondidas.Contains(janela) Then Continue For
            If janela.GetType().Name = "MessageBoxForm" Then
                respondidas.Add(janela)
                Mensagens.Add(CStr(Campo(janela, "msgbox_text")))
                janela.DialogResult = DialogResult.OK
            Else
                Dim i As Integer = acoes.FindIndex(Function(a) a.Key = janela.GetType().Name)
                If i < 0 Then Continue For
                Dim acao As Action(Of Form) = acoes(i).Value
                acoes.RemoveAt(i)
                ' Posted, so that the action may wait in a window of its own while this timer goes on.
                janela.BeginInvoke(acao, janela)
            End If
        Next
    End Sub

    Public Shared Function Campo(ByVal Objeto As Object, ByVal Nome As String) As Object
        Dim tipo As Type = Objeto.GetType()
        Do While tipo.GetField(Nome, BindingFlags.NonPublic Or BindingFlags.Instance) Is Nothing
            tipo = tipo.BaseType
        Loop
        Return tipo.GetField(Nome, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Objeto)
    End Function

    Public Shared Function Controle(Of T As Control)(ByVal Janela As Control, ByVal Nome As String) As T
        Return CType(Janela.Controls.Find(Nome, True).Single(), T)
    End Function

    Public Shared Sub Clica(ByVal Janela As Control, ByVal Nome As String)
        Dim alvo As Control = Controle(Of Control)(Janela, Nome)
        If TypeOf alvo Is LinkLabel Then
            Dim link As LinkLabel = CType(alvo, LinkLabel)
            GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Else
            CType(alvo, Button).PerformClick()
        End If
    End Sub

    ''' <summary>Types the file's path into an open or save dialog and accepts it.</summary>
    Public Shared Sub EscolheArquivo(ByVal Janela As Form, ByVal Arquivo As String)
        Dim dialogo As Object = Campo(Janela, "owner")
        CType(Campo(dialogo, "fileNameComboBox"), ComboBox).Text = Arquivo
        GetType(FileDialog).GetMethod("OnClickOpenSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialogo, {Nothing, EventArgs.Empty})
    End Sub

    Public Shared Sub Espera(ByVal Milissegundos As Integer)
        Dim fim As Date = Now.AddMilliseconds(Milissegundos)
        Do While Now < fim
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        relogio.Dispose()
    End Sub
End Class
