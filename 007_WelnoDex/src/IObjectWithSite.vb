Imports System.Runtime.InteropServices

#Region "COM INTERFACES"
''' <summary>
''' GUID, IUnknown base and method order must match the system IObjectWithSite vtable.
''' </summary>
<ComVisible(True), _
Guid("FC4801A3-2BA9-11CF-A229-00AA003D7352"), _
InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
 Public Interface IObjectWithSite 'To be consistent with the GUIDs and interface declarations from the C# SHDocVw.dll, createing interfaces for IObjectWithSite

    ''' <summary>
    ''' PreserveSig returns the HRESULT as Integer rather than throwing.
    ''' </summary>
    <PreserveSig()> _
    Function SetSite( _
        <MarshalAs(UnmanagedType.IUnknown)> ByVal site As Object) _
    As Integer
    <PreserveSig()> _
   Function GetSite( _
   ByRef guid As Guid, ByRef ppvSite As IntPtr) _
   As Integer
End Interface
#End Region
