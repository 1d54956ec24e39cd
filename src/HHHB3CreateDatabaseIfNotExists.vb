' An Entity Framework initializer that builds the hhhb3_model database only when none exists, and
' then seeds it once with starter rows so that a new database opens with usable defaults.
Option Explicit On
Option Strict Off

Imports System.Data.Entity

Public Class HHHB3CreateDatabaseIfNotExists
    Inherits CreateDatabaseIfNotExists(Of hhhb3_model)
    Protected Overrides Sub Seed(context As hhhb3_model)

        With context
            .m_person_v01.Add(New person_v01 With {.bezeichnung = "---", .predefined = True, .aktiv = True})
            .m_receiver_v01.Add(New receiver_v01 With {.bezeichnung = "---", .predefined = True, .aktiv = True})
            .m_trans_status_v01.Add(New trans_status_v01 With {.bezeichnung = "---", .predefined = True, .aktiv = True})
            .m_folder_v01.Add(New folder_v01 With {.bezeichnung = "Neuer Ordner", .aktiv = True})
            ' parent_folder_id 1 points at the folder added just above, which is the only folder
            ' row in the freshly created database.
            .m_konto_v01.Add(New konto_v01 With {.bezeichnung = "Neues Konto", .aktiv = True, .in_vermoegen = True, .parent_folder_id = 1})
        End With

        MyBase.Seed(context)
    End Sub
End Class
