' Supplies the DevExpress printing LinkBase that describes what to print.
Imports DevExpress.Xpf.Printing

Public Interface IPrintable

    Function PrintableLink() As LinkBase

End Interface
