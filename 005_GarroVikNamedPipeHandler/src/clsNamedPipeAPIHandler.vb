' Declares Win32 kernel32 named-pipe functions through platform invoke, so the client and server
' classes can open, create, connect, wait on and disconnect pipes. Every declaration sets
' SetLastError, so callers can read the failure code with Marshal.GetLastWin32Error, as Connect
' and ListenForClients do. Handles come back as SafeFileHandle, which lets the callers wrap them
' in a FileStream.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' Because this is a Module, its functions are called unqualified from the other files. A
''' ConnectNamedPipe result of zero means failure, and the cause is then read from the last Win32
''' error.
''' </summary>
Module clsNamedPipeAPIHandler
    ' Needed for CreateFile
    <DllImport("kernel32.dll", SetLastError:=True)>
    Public Function CreateFile(filename As String,
                               access As UInteger,
                               share As UInteger,
                               securityAttributes As IntPtr,
                               creationDisposition As UInteger,
                               flagsAndAttributes As UInteger,
                               templateFile As IntPtr) As SafeFileHandle
    End Function

    ' Needed for CreateNamedPipe
    <DllImport("kernel32.dll", SetLastError:=True)>
    Public Function CreateNamedPipe(pipeName As String, dwOpenMode As UInteger,
                                    dwPipeMode As UInteger, nMaxInstances As UInteger,
                                    nOutBufferSize As UInteger, nInBufferSize As UInteger,
                                    nDefaultTimeOut As UInteger,
                                    lpSecurityAttributes As IntPtr) As SafeFileHandle
    End Function

    ' Needed for ConnectNamedPipe
    <DllImport("kernel32.dll", SetLastError:=True)>
    Public Function ConnectNamedPipe(hNamedPipe As SafeFileHandle, lpOverlapped As IntPtr) As UInteger
    End Function
    ' Needed for DisconnectNamedPipe
    <DllImport("kernel32.dll", SetLastError:=True)>
    Public Function DisconnectNamedPipe(hNamedPipe As SafeFileHandle) As Long
    End Function
    ' Needed for WaitNamedPipe
    <DllImport("kernel32.dll", SetLastError:=True)>
    Public Function WaitNamedPipe(lpNamedPipeName As String, nTimeOut As UInteger) As Boolean
    End Function


End Module
