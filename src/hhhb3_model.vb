Imports System.Data.Entity

''' <summary>
''' The program's database (EF6 Code First) in the file named by the connection string
''' "hhhb3_model", which mod_dbhelper.set_db points at the database in use. A missing database
''' is created with the seed rows of HHHB3CreateDatabaseIfNotExists.
''' </summary>
Public Class hhhb3_model
    Inherits DbContext

    Shared Sub New()
        Database.SetInitializer(New HHHB3CreateDatabaseIfNotExists)
    End Sub

    Public Sub New()
        MyBase.New("name=hhhb3_model")
    End Sub

    Public Overridable Property m_category_v01 As DbSet(Of category_v01)
    Public Overridable Property m_folder_v01 As DbSet(Of folder_v01)
    Public Overridable Property m_konto_v01 As DbSet(Of konto_v01)
    Public Overridable Property m_message_v01 As DbSet(Of message_v01)
    Public Overridable Property m_person_v01 As DbSet(Of person_v01)
    Public Overridable Property m_receiver_v01 As DbSet(Of receiver_v01)
    Public Overridable Property m_report_base_v01 As DbSet(Of report_base_v01)
    Public Overridable Property m_savingtargets_v01 As DbSet(Of savingtargets_v01)
    Public Overridable Property m_settings As DbSet(Of settings)
    Public Overridable Property m_tags_v01 As DbSet(Of tags_v01)
    Public Overridable Property m_trans_2_kat As DbSet(Of trans_2_kat)
    Public Overridable Property m_trans_status_v01 As DbSet(Of trans_status_v01)
    Public Overridable Property m_trans_tag_v01 As DbSet(Of trans_tag_v01)
    Public Overridable Property m_trans_typ_v01 As DbSet(Of trans_typ_v01)
    Public Overridable Property m_transactions_repeat_v01 As DbSet(Of transactions_repeat_v01)
    Public Overridable Property m_transactions_template_v01 As DbSet(Of transactions_template_v01)
    Public Overridable Property m_transactions_v01 As DbSet(Of transactions_v01)
    Public Overridable Property m_transrep_2_kat As DbSet(Of transrep_2_kat)
    Public Overridable Property m_transtemp_2_kat As DbSet(Of transtemp_2_kat)
    Public Overridable Property m_budget_v01 As DbSet(Of budget_v01)
    Public Overridable Property m_bookjournal_v01 As DbSet(Of bookjournal_v01)
    Public Overridable Property m_bookjournal_import_definition_v01 As DbSet(Of bookjournal_import_definition_v01)
    Public Overridable Property m_searchdefinition_v01 As DbSet(Of searchdefinition_v01)
    Public Overridable Property m_documents_v01 As DbSet(Of documents_v01)
    Public Overridable Property m_widgets_v01 As DbSet(Of widgets_v01)

    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        ' A booking and a journal entry link one to one; the link is stored with the booking.
        modelBuilder.Entity(Of transactions_v01)().HasOptional(Function(t) t.nv_journal).WithOptionalDependent(Function(j) j.nv_transaction)
    End Sub

End Class
