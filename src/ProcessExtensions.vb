Imports System.Diagnostics
Imports System.Runtime.InteropServices

Public Class ProcessExtensions

    ''' <summary>
    ''' Find out the name of the exe that runs with the specified pid
    ''' </summary>
    ''' <param name="pid"></param>
    ''' <returns></returns>
    Private Shared Function FindIndexedProcessName(pid As Integer) As String
        ' Same-named processes appear as performance-counter instances "name", "name#1", "name#2"
        ' and so on. Each instance is matched on its ID Process value.
        Try
            Dim processName As String = Process.GetProcessById(pid).ProcessName
            Dim processesByName As Process() = Process.GetProcessesByName(processName)
            Dim processIndexdName As String = Nothing

            For index As Integer = 0 To processesByName.Length - 1
                processIndexdName = If(index = 0, processName, processName & "#" & index)

                Dim processId As New PerformanceCounter("Process", "ID Process", processIndexdName)

                If CInt(processId.NextValue()) = pid Then
                    Return processIndexdName
                End If
            Next

            ' When no instance matches, this returns the last instance name tried, which belongs
            ' to another process.
            Return processIndexdName
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function FindPidFromIndexedProcessName(indexedProcessName As String) As Process
        ' "Creating Process ID" gives the parent's pid. GetProcessById throws if that process is
        ' no longer running.
        Dim parentId As New PerformanceCounter("Process", "Creating Process ID", indexedProcessName)
        Return Process.GetProcessById(CInt(parentId.NextValue()))
    End Function

    Public Shared Function GetParentProcess(process As Process) As Process
        Try
            Return FindPidFromIndexedProcessName(FindIndexedProcessName(process.Id))
        Catch When IO.File.Exists("/proc/" & process.Id & "/stat")
            ' Where the counters give no parent (pid 0), the parent's pid is the second field after
            ' the ")" that closes the process name in /proc/<pid>/stat.
            Dim stat As String = IO.File.ReadAllText("/proc/" & process.Id & "/stat")
            Return Process.GetProcessById(CInt(stat.Substring(stat.LastIndexOf(")"c) + 2).Split(" "c)(1)))
        End Try
    End Function

    Public Shared Function GetParentProcessName(process As Process) As String
        Return GetParentProcess(process).ProcessName
    End Function


End Class
