' Collects the PCDLRN.Application classes registered under HKEY_CLASSES_ROOT. First the 32-bit
' registry view is scanned for every key name containing that text. For each such key, the CLSID
' and its LocalServer32 path are read, and the 64-bit view is then searched under the same CLSIDs
' for the 64-bit path. The unversioned key only supplies the CLSID that marks the current entry
' and is not listed itself. Instances come only from the shared factory, whose private constructor
' reads the list at once; Refresh reads it again.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports Microsoft.Win32
Imports Microsoft.VisualBasic

Imports System.Linq


Namespace Garrolor.Automation

Public Class RegisteredPcdlrnVersions
  Implements IRegisteredPcdlrnVersions

  Private _RegisterdVersions As List(Of IRegInfo)

  ''' <summary>
  ''' Set only inside the class; it can be Nothing when the 64-bit step returns Nothing, which is
  ''' why the getters below read again in that case.
  ''' </summary>
  Public Property RegisterdVersions As List(Of IRegInfo)
    Get
      Return _RegisterdVersions
    End Get
    Private Set(value As List(Of IRegInfo))
      _RegisterdVersions = value
    End Set
  End Property

    ''' <summary>
    ''' The only way to get an instance, since the constructor is private; the returned object has
    ''' already read the registry.
    ''' </summary>
    Public Shared Function CreateRegisteredPcdlrnVersions() As IRegisteredPcdlrnVersions
    Return New RegisteredPcdlrnVersions
    End Function


    Public ReadOnly Property CurrentVersion As IRegInfo Implements IRegisteredPcdlrnVersions.CurrentVersion
        Get
            If RegisterdVersions Is Nothing Then RegisterdVersions = ReadPcdlrnApplicationInfoList()
            ' Returns the first entry whose CLSID matched that of the unversioned key, or Nothing
            ' when none did.
            Return RegisterdVersions.FirstOrDefault(Function(i_Info) i_Info.IsCurrent)
        End Get
    End Property

    Private Sub New()
    RegisterdVersions = ReadPcdlrnApplicationInfoList()
    End Sub


    Public Sub Refresh() Implements IRegisteredPcdlrnVersions.Refresh
    RegisterdVersions = ReadPcdlrnApplicationInfoList()
  End Sub

  Public ReadOnly Property HasMoreThanOnePCDMIS() As Boolean Implements IRegisteredPcdlrnVersions.HasMoreThanOnePCDMIS
    Get
      If RegisterdVersions Is Nothing Then RegisterdVersions = ReadPcdlrnApplicationInfoList()

      ' Two or more entries always count as more than one; a single entry counts only when it has
      ' both a 32-bit and a 64-bit server path, and an empty list gives False.
      If RegisterdVersions.Count > 1 Then
        Return True
      Else
        If RegisterdVersions.Count = 1 Then
          Return RegisterdVersions(0).Has32BitServer AndAlso RegisterdVersions(0).Has64BitServer
        Else
          Return False
        End If
      End If
    End Get
  End Property

  Private Function ReadPcdlrnApplicationInfoList() As List(Of IRegInfo)
    Dim al_Tmp As List(Of IRegInfo) = ReadPcdlrnApplicationInfoList32Bit()

    Return UpdatePcdlrnApplicationInfoList64Bit(al_Tmp)
  End Function

  ''' <summary>
  ''' Opens i_S under the root and reads the default value of its CLSID subkey; returns Nothing when
  ''' the key, the subkey or that value is missing, otherwise a RegInfo with the 32-bit server path.
  ''' </summary>
  Private Function FindRegistryInfo(ByVal i_S As String, ByRef i_TheRootKey As RegistryKey, ByVal i_CurrentClassId As String) As IRegInfo
    Dim lo_pri As RegInfo = Nothing
    Dim lb_IsCurrent As Boolean = i_S.Equals("PCDLRN.Application") ' compare against known values, not on translated string

    'versioning info
    Dim lo_vRKey As RegistryKey = i_TheRootKey.OpenSubKey(i_S)
    If Not lo_vRKey Is Nothing Then
      'get clsid information
      Dim lo_cRKey As RegistryKey = lo_vRKey.OpenSubKey("CLSID")
      If Not lo_cRKey Is Nothing Then
        Dim ls_clsid As String = CStr(lo_cRKey.GetValue(""))
        If Object.Equals(ls_clsid, Nothing) Then
          ls_clsid = "Unknown"
        Else
          ' IsCurrent when this CLSID equals the unversioned key's, ignoring case; while the
          ' unversioned key itself is read, i_CurrentClassId is still empty, so it is not marked.
          lo_pri = CreateRegInfo32(i_S, ls_clsid, ls_clsid.Equals(i_CurrentClassId, StringComparison.InvariantCultureIgnoreCase), i_TheRootKey)
        End If
        lo_cRKey.Close()
      End If

      lo_vRKey.Close()
    End If

    Return lo_pri
  End Function

  Private Function ReadPcdlrnApplicationInfoList32Bit() As List(Of IRegInfo)

    Dim lo_theRootKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry32)
    Dim lo_pri As IRegInfo
    Dim lo_regInfoList As List(Of IRegInfo) = New List(Of IRegInfo)
    Dim ls_subKeys() As String = lo_theRootKey.GetSubKeyNames()
    Dim ls_CurrentClassId As String = ""
    ' Substring match, so any key name containing the text is a candidate, including the
    ' unversioned key, which the loop below leaves out.
    Dim thePcdLrnApps = ls_subKeys.Where(Function(i_S) i_S.Contains("PCDLRN.Application"))

    ' The unversioned key is read before the loop because its CLSID is what marks the current
    ' versioned entry.
    lo_pri = FindRegistryInfo("PCDLRN.Application", lo_theRootKey, ls_CurrentClassId)
    If Not lo_pri Is Nothing Then
      ls_CurrentClassId = lo_pri.ClassId
    End If

    For Each ls_S As String In thePcdLrnApps.Where(Function(i_S) Not i_S.Equals("PCDLRN.Application"))

      lo_pri = FindRegistryInfo(ls_S, lo_theRootKey, ls_CurrentClassId)
      If Not lo_pri Is Nothing Then
        lo_regInfoList.Add(lo_pri)
      End If

    Next

        lo_theRootKey.Close()
        Return lo_regInfoList

    End Function

    ''' <summary>
    ''' Reads CLSID\{i_ClassId}\LocalServer32 under the given root and returns its default value
    ''' with the surrounding double quotes trimmed; the result is empty when a key is missing or the
    ''' value has fewer than two characters.
    ''' </summary>
    Private Function GetLocalServerPath(i_TheRootKey As RegistryKey, i_ClassId As String) As String
        'get clsid information
        Dim lo_cRKey As RegistryKey = i_TheRootKey.OpenSubKey("CLSID")
        Dim ls_LocalServerPath As String = ""
        If Not lo_cRKey Is Nothing Then
            Dim lo_classKey As RegistryKey = lo_cRKey.OpenSubKey(i_ClassId)
            If Not lo_classKey Is Nothing Then
                Dim lo_localServerKey As RegistryKey = lo_classKey.OpenSubKey("LocalServer32")
                Dim localServer As String = CStr(lo_localServerKey?.GetValue("")) 'This contains the path to a server EXE path.
                If Not Object.Equals(localServer, Nothing) AndAlso localServer.Length > 1 Then
                    ls_LocalServerPath = localServer.Trim(Chr(&H22))
                End If
                lo_classKey.Close()
            End If

            lo_cRKey.Close()
        End If

        Return ls_LocalServerPath
    End Function

    Private Function CreateRegInfo32(i_Name As String, i_ClassId As String, i_IsCurrent As Boolean, i_TheRootKey As RegistryKey) As RegInfo
        Dim ls_LocalServerPath As String = GetLocalServerPath(i_TheRootKey, i_ClassId)
        Return New RegInfo With {
          .Name = i_Name,
          .ClassId = i_ClassId,
          .IsCurrent = i_IsCurrent,
          .LocalServerPath_x32 = ls_LocalServerPath
          }

    End Function

    ''' <summary>
    ''' Fills LocalServerPath_x64 of each entry in place from the 64-bit view under the same CLSID;
    ''' a 32-bit-only entry gets an empty path, so Has64BitServer is False for it.
    ''' </summary>
    Private Function UpdatePcdlrnApplicationInfoList64Bit(i_TheList As List(Of IRegInfo)) As List(Of IRegInfo)
        If i_TheList Is Nothing Then
            Return Nothing
        End If
        'get the 64 bit keys
        Dim theRootKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry64)
        If theRootKey Is Nothing Then
            Return Nothing
        End If

        For Each item As IRegInfo In i_TheList

            item.LocalServerPath_x64 = GetLocalServerPath(theRootKey, item.ClassId)

        Next

        theRootKey.Close()

        Return i_TheList
    End Function

End Class
End Namespace
