' The payroll screens (Sueldos, a library of their own) set the controls of frmMensaje,
' VerInformes and Texto as the program's own forms do.
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("Sueldos")>
