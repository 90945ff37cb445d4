' Keeps one shared JK_Form_Status, JK_Form_Autor and JK_Progress instance for program-wide use.
Imports JK_Bibliotekax_4

Module Module_JK_Import_DorreLor

    Public Form_Status As New JK_Form_Status
    Public Form_Autor As New JK_Form_Autor
    Public JK_Progres As New JK_Progress

End Module
