' Stands in for the controlling program that drives VDM10NET: it connects to the driver's WCF duplex
' service, sends the ops it reads from standard input, one per line ("Op arg1 arg2 ...", op names
' case-insensitive, array elements comma-separated, a quoted "..." argument may hold spaces), and
' prints each result, ByRef value and callback. Missing trailing optional arguments take their
' declared defaults; missing required ByRef arguments start as Nothing/0.
Imports System.Globalization
Imports System.Reflection
Imports System.ServiceModel
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' Reads each line, matches its first word against the methods of iDriver through reflection,
''' converts the other words to the parameter types with the invariant culture and invokes the
''' method on the proxy. Say's lock keeps callback output from interleaving with results. Before
''' Initialize the shared InitDoneSignal is reset, and after the call the client waits up to 60 s
''' for the InitDone callback to set it. A failed call aborts the channel and reconnects when its
''' exception is not a FaultException or the channel is no longer Opened. When input ends, Main
''' pauses 2 s and then closes the channel, aborting it if closing throws.
''' </summary>
<CallbackBehavior(ConcurrencyMode:=ConcurrencyMode.Multiple, UseSynchronizationContext:=False)>
Public Class Callbacks
    Implements IDriverDuplexCallBack

    Public Shared ReadOnly InitDoneSignal As New ManualResetEvent(False)

    Public Sub UpdateStatus(stat As String, progress As Double) Implements IDriverDuplexCallBack.UpdateStatus
        Client.Say("callback UpdateStatus: stat=" & Client.Show(stat) & " progress=" & Client.Show(progress))
    End Sub

    Public Sub MoveLens(eqn As Double) Implements IDriverDuplexCallBack.MoveLens
        Client.Say("callback MoveLens: eqn=" & Client.Show(eqn))
    End Sub

    Public Sub LEDDimmer(lednum As Byte, pwr As Single) Implements IDriverDuplexCallBack.LEDDimmer
        Client.Say("callback LEDDimmer: lednum=" & Client.Show(lednum) & " pwr=" & Client.Show(pwr))
    End Sub

    Public Sub TurnLEDON(LedNum As Byte) Implements IDriverDuplexCallBack.TurnLEDON
        Client.Say("callback TurnLEDON: LedNum=" & Client.Show(LedNum))
    End Sub

    Public Sub InitDone() Implements IDriverDuplexCallBack.InitDone
        Client.Say("callback InitDone")
        InitDoneSignal.Set()
    End Sub
End Class

Public Module Client
    Private ReadOnly ConsoleLock As New Object
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private Factory As DuplexChannelFactory(Of iDriver)
    Private Proxy As iDriver

    Public Sub Say(text As String)
        SyncLock ConsoleLock
            Console.WriteLine(text)
            Console.Out.Flush()
        End SyncLock
    End Sub

    Public Function Show(value As Object) As String
        If value Is Nothing Then Return "(nothing)"
        If TypeOf value Is Array Then
            Dim parts As New List(Of String)
            For Each item As Object In DirectCast(value, Array)
                parts.Add(Show(item))
            Next
            Return String.Join(",", parts)
        End If
        Return Convert.ToString(value, Inv)
    End Function

    Private Function ToType(text As String, t As Type) As Object
        If t.IsArray Then
            Dim items As String() = If(text = "", New String() {}, text.Split(","c))
            Dim arr As Array = Array.CreateInstance(t.GetElementType(), items.Length)
            For i As Integer = 0 To items.Length - 1
                arr.SetValue(ToType(items(i).Trim(), t.GetElementType()), i)
            Next
            Return arr
        End If
        If t Is GetType(String) Then Return text
        Return Convert.ChangeType(text, t, Inv)
    End Function

    Private Sub Connect()
        Factory = New DuplexChannelFactory(Of iDriver)(New InstanceContext(New Callbacks()), "VDM10NET")
        Proxy = Factory.CreateChannel()
        DirectCast(Proxy, ICommunicationObject).Open()
        Proxy.SetCallback()
    End Sub

    Private Sub RunLine(line As String)
        Dim words As New List(Of String)
        For Each m As Match In Regex.Matches(line, """([^""]*)""|(\S+)")
            words.Add(If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value))
        Next
        If words.Count = 0 Then
            Say("(blank line)")
            Return
        End If
        Dim op As MethodInfo = Nothing
        For Each mi As MethodInfo In GetType(iDriver).GetMethods()
            If String.Equals(mi.Name, words(0), StringComparison.OrdinalIgnoreCase) Then op = mi
        Next
        If op Is Nothing Then
            Say(words(0) & ": unknown op")
            Return
        End If
        Dim pars As ParameterInfo() = op.GetParameters()
        Dim args(pars.Length - 1) As Object
        Try
            If words.Count - 1 > pars.Length Then Throw New ArgumentException("too many arguments")
            For i As Integer = 0 To pars.Length - 1
                Dim t As Type = pars(i).ParameterType
                If t.IsByRef Then t = t.GetElementType()
                If i + 1 < words.Count Then
                    args(i) = ToType(words(i + 1), t)
                ElseIf pars(i).IsOptional Then
                    args(i) = pars(i).DefaultValue
                ElseIf pars(i).ParameterType.IsByRef Then
                    args(i) = If(t.IsValueType, Activator.CreateInstance(t), Nothing)
                Else
                    Throw New ArgumentException("missing argument " & pars(i).Name)
                End If
            Next
        Catch ex As Exception
            Say(op.Name & ": bad arguments (" & ex.Message & "); usage: " & op.Name & " " &
                String.Join(" ", Array.ConvertAll(pars, Function(p) p.Name)))
            Return
        End Try

        If op.Name = "Initialize" Then Callbacks.InitDoneSignal.Reset()
        Dim result As Object
        Try
            result = op.Invoke(Proxy, args)
        Catch tie As TargetInvocationException
            Dim ex As Exception = If(tie.InnerException, tie)
            Say(op.Name & ": fault: " & ex.Message)
            ' A timeout or broken channel leaves the session unusable (Mono does not always mark it
            ' Faulted): start a new one. A FaultException keeps the session.
            Dim co = DirectCast(Proxy, ICommunicationObject)
            If Not TypeOf ex Is FaultException OrElse co.State <> CommunicationState.Opened Then
                Say("(" & ex.GetType().Name & ", channel " & co.State.ToString() & "; reconnecting)")
                co.Abort()
                Try
                    Connect()
                Catch cex As Exception
                    Say("(reconnect failed: " & cex.Message & ")")
                End Try
            End If
            Return
        End Try

        Dim out As New List(Of String)
        If op.ReturnType IsNot GetType(Void) Then out.Add("return=" & Show(result))
        For i As Integer = 0 To pars.Length - 1
            If pars(i).ParameterType.IsByRef Then out.Add(pars(i).Name & "=" & Show(args(i)))
        Next
        Say(op.Name & ": " & If(out.Count = 0, "ok", String.Join(" ", out)))

        If op.Name = "Initialize" Then
            If Not Callbacks.InitDoneSignal.WaitOne(TimeSpan.FromSeconds(60)) Then
                Say("Initialize: no InitDone within 60 s")
            End If
        End If
    End Sub

    Public Function Main() As Integer
        Try
            Connect()
        Catch ex As Exception
            Say("cannot connect: " & ex.Message)
            Return 1
        End Try
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            RunLine(line)
            line = Console.ReadLine()
        End While
        Thread.Sleep(2000) ' late callbacks
        Try
            DirectCast(Proxy, ICommunicationObject).Close(TimeSpan.FromSeconds(5))
        Catch
            DirectCast(Proxy, ICommunicationObject).Abort()
        End Try
        Return 0
    End Function
End Module
