<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Inicio
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Zalvonor_mensajes_whatsappDataSet = New EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSet()
        Me.RegistroBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.RegistroTableAdapter = New EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSetTableAdapters.RegistroTableAdapter()
        Me.TableAdapterManager1 = New EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSetTableAdapters.TableAdapterManager()
        Me.Creditos_DisponiblesBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.Creditos_DisponiblesTableAdapter = New EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSetTableAdapters.Creditos_DisponiblesTableAdapter()
        Me.ActualizacionesBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ActualizacionesTableAdapter = New EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSetTableAdapters.ActualizacionesTableAdapter()
        CType(Me.Zalvonor_mensajes_whatsappDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RegistroBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Creditos_DisponiblesBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActualizacionesBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Zalvonor_mensajes_whatsappDataSet
        '
        Me.Zalvonor_mensajes_whatsappDataSet.DataSetName = "zalvonor_mensajes_whatsappDataSet"
        Me.Zalvonor_mensajes_whatsappDataSet.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'RegistroBindingSource
        '
        Me.RegistroBindingSource.DataMember = "Registro"
        Me.RegistroBindingSource.DataSource = Me.Zalvonor_mensajes_whatsappDataSet
        '
        'RegistroTableAdapter
        '
        Me.RegistroTableAdapter.ClearBeforeFill = True
        '
        'TableAdapterManager1
        '
        Me.TableAdapterManager1.ActualizacionesTableAdapter = Nothing
        Me.TableAdapterManager1.BackupDataSetBeforeUpdate = False
        Me.TableAdapterManager1.Creditos_DisponiblesTableAdapter = Nothing
        Me.TableAdapterManager1.RegistroTableAdapter = Me.RegistroTableAdapter
        Me.TableAdapterManager1.telefonosTableAdapter = Nothing
        Me.TableAdapterManager1.UpdateOrder = EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSetTableAdapters.TableAdapterManager.UpdateOrderOption.InsertUpdateDelete
        '
        'Creditos_DisponiblesBindingSource
        '
        Me.Creditos_DisponiblesBindingSource.DataMember = "Creditos_Disponibles"
        Me.Creditos_DisponiblesBindingSource.DataSource = Me.Zalvonor_mensajes_whatsappDataSet
        '
        'Creditos_DisponiblesTableAdapter
        '
        Me.Creditos_DisponiblesTableAdapter.ClearBeforeFill = True
        '
        'ActualizacionesBindingSource
        '
        Me.ActualizacionesBindingSource.DataMember = "Actualizaciones"
        Me.ActualizacionesBindingSource.DataSource = Me.Zalvonor_mensajes_whatsappDataSet
        '
        'ActualizacionesTableAdapter
        '
        Me.ActualizacionesTableAdapter.ClearBeforeFill = True
        '
        'Inicio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(199, 82)
        Me.Name = "Inicio"
        Me.Text = "Inicio"
        CType(Me.Zalvonor_mensajes_whatsappDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RegistroBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Creditos_DisponiblesBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActualizacionesBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Zalvonor_mensajes_whatsappDataSet As EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSet
    Friend WithEvents RegistroBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents RegistroTableAdapter As EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSetTableAdapters.RegistroTableAdapter
    Friend WithEvents TableAdapterManager1 As EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSetTableAdapters.TableAdapterManager
    Friend WithEvents Creditos_DisponiblesBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents Creditos_DisponiblesTableAdapter As EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSetTableAdapters.Creditos_DisponiblesTableAdapter
    Friend WithEvents ActualizacionesBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents ActualizacionesTableAdapter As EnvioMasivoWhatsApp.zalvonor_mensajes_whatsappDataSetTableAdapters.ActualizacionesTableAdapter
End Class
