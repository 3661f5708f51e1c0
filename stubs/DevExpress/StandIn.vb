' Stand-in for the DevExpress WinForms suite: plain WinForms controls under the DevExpress names.
