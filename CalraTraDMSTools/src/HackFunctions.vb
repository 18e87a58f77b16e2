Imports CalraTra.DMSManager.IniFile
Imports System.IO
Imports CalraTra.DMSManager

''' <summary>
''' Reads the patch file list. Must be built through New(StartupPath), which creates the tools used
''' for logging.
''' </summary>
Public Class HackFunctions


       Private LocalDMSTools As DMS_CommonTools
       Private m_StartupPath As String = ""




       'Reads the list of Patch files from the Patch INI file
       Public Sub LoadPatchFileList(ByVal PatchINIFile As CalraTra.DMSManager.IniFile, ByRef PatchFileArray() As String, ByVal LogDir As String, ByVal LogFile As String)
           Dim FileCount As Integer
           Dim ActualFiles As Integer
           ' Seeded with a non-empty value so the loop body runs at least once.
           Dim UserPatch As String = "<DUMMY>"


           FileCount = 0
           ActualFiles = 0
           ' Stays Nothing when there is no File1 entry, so callers must check for Nothing.
           PatchFileArray = Nothing

           'Get the list of Patch files from the INI file
           Do While UserPatch <> ""
               ' Keys are read as File1, File2 and so on. The first missing or empty key ends the
               ' loop, and any keys after a gap are ignored.
               FileCount += 1
               'Is there another Patch file?
               UserPatch = PatchINIFile.GetString("Files", "File" & FileCount, "")
               If UserPatch > "" Then
                   'Read in the file name
                   ActualFiles += 1

                   'Redim the array to hold the extra path
                   ReDim Preserve PatchFileArray(ActualFiles)
                   ' Element 0 is never filled. With three files the array has four elements and
                   ' the names are at 1 to 3.
                   PatchFileArray(ActualFiles) = UserPatch
                   LocalDMSTools.AppendToLog(LogDir, LogFile, vbTab & "File " & ActualFiles & ": " & UserPatch)

               End If
           Loop

       End Sub





       '**************************************************
       'Function:	HackFunctions      (Public Sub New)
       'Purpose:	Constructor for the class  
       '			
       'Accepts:	StartupPath: the application's startup path
       '			
       'Remarks:	none
       '*************************************************
       Public Sub New(ByVal StartupPath As String)

           'Get the startup path
           m_StartupPath = StartupPath

           LocalDMSTools = New DMS_CommonTools(StartupPath)

       End Sub


   End Class
