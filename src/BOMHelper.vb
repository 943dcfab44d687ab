Imports System.Windows

Imports gssComponents
Imports gssComponents.Data
Imports gssComponents.Xml
Imports gssComponents.Controls
Imports gssComponents.WinForms
Imports gssComponents.Colors

Imports DevExpress

Public Module BOMHelper
    ''' <summary>
    ''' Members take values from 0 in declaration order, so inserting or reordering one renumbers
    ''' every member after it.
    ''' </summary>
    Enum FieldCols
        'Item,Batch,Part_Number_Item,Part_Exchange_Item,Category
            PartNo
            Location
            Parent
            Job
            Suffix
                       '"Batch" --> Sequence
            Sequence 'Sub Job
            Description
            LMO
            Quantity
            UM
            Source
            DateDue 'Due to be Purch On, Mfg On, Issued, Bld on
            PO
            Status
            LineType 'Master,Component
          
    End Enum


End Module
