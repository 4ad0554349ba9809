' Declares the COM enumerator of IUnknown pointers by its fixed interface ID, so native
' enumerators can be stepped, skipped, reset and cloned from .NET.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

<ComImport>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
<Guid("00000100-0000-0000-C000-000000000046")>
Friend Interface IUnknownEnumerator
    ''' <summary>
    ''' PreserveSig hands back the COM status as ComResult instead of throwing, so callers must
    ''' check each result themselves.
    ''' </summary>
    <MethodImpl(MethodImplOptions.PreserveSig)>
    Function [Next](ByVal count As UInteger, ByRef elements As IntPtr, ByRef fetched As UInteger) As ComResult
    <MethodImpl(MethodImplOptions.PreserveSig)>
    Function Skip(ByVal count As UInteger) As ComResult
    <MethodImpl(MethodImplOptions.PreserveSig)>
    Function Reset() As ComResult
    <MethodImpl(MethodImplOptions.PreserveSig)>
    Function Clone(<Out> ByRef enumerator As IUnknownEnumerator) As ComResult
End Interface
