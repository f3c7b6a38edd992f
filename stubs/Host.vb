' Stand-in for the host program's project runtime: it opens a project folder (project.xml, forms\*.xml),
' keeps the bindings of events to the parts' handlers ("part:Handler") and raises them.
Imports System.Reflection
Imports System.Xml.Linq

Namespace Foxtable
    Partial Public Module Host
        Private ReadOnly _bindings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _assemblies As New Dictionary(Of String, Assembly)

        ''' <summary>The project.xml of the open project.</summary>
        Public Property ProjectXml As XElement

        ''' <summary>Binds an event of a target (a table name, "form" or "form/control") to "part:Handler".</summary>
        Public Sub Bind(target As String, eventName As String, handler As String)
            If String.IsNullOrEmpty(handler) Then Return
            _bindings(target & "|" & eventName) = handler
        End Sub

        Public Function IsBound(target As String, eventName As String) As Boolean
            Return _bindings.ContainsKey(target & "|" & eventName)
        End Function

        ''' <summary>Raises the handler bound to an event; False when none is bound.</summary>
        Public Function Fire(target As String, eventName As String, e As Object, Optional sender As Object = Nothing) As Boolean
            Dim handler As String = Nothing
            If Not _bindings.TryGetValue(target & "|" & eventName, handler) Then Return False
            Invoke(handler, e, sender)
            Return True
        End Function

        ''' <summary>Calls "part:Handler" with the event's arguments, with none for handlers that take none, and as
        ''' (sender, EventArgs.Empty) for a WinForms-style handler (the sender: the WinForms control).</summary>
        Public Sub Invoke(handler As String, e As Object, Optional sender As Object = Nothing)
            Dim m As MethodInfo = Resolve(handler)
            Dim args As Object()
            Select Case m.GetParameters().Length
                Case 0 : args = {}
                Case 2 : args = {sender, EventArgs.Empty}
                Case Else : args = {e}
            End Select
            Try
                m.Invoke(Nothing, args)
            Catch ex As TargetInvocationException
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            End Try
        End Sub

        Public Function Resolve(handler As String) As MethodInfo
            Dim parts = handler.Split(":"c)
            Dim asm As Assembly = Nothing
            If Not _assemblies.TryGetValue(parts(0), asm) Then
                asm = Assembly.Load("Part" & parts(0))
                _assemblies(parts(0)) = asm
            End If
            For Each t In asm.GetTypes()
                If t.Name = "UserCode" Then
                    Dim m = t.GetMethod(parts(1), BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.IgnoreCase)
                    If m IsNot Nothing Then Return m
                End If
            Next
            Throw New MissingMethodException("Part" & parts(0), parts(1))
        End Function

        Public Sub ClearBindings()
            _bindings.Clear()
        End Sub
    End Module
End Namespace
