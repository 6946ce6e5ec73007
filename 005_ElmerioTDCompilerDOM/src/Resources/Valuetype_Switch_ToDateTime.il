  // <CLASS-NAME>: a <CONTROL-TYPE> whose value is read and written as DateTime.
  .method public hidebysig specialname instance valuetype [mscorlib]System.DateTime get_Value() cil managed
  {
    .maxstack  8
    ldarg.0
    call       instance string [System.Windows.Forms]System.Windows.Forms.Control::get_Text()
    call       valuetype [mscorlib]System.DateTime [mscorlib]System.DateTime::Parse(string)
    ret
  }
  .method public hidebysig specialname instance void set_Value(valuetype [mscorlib]System.DateTime 'value') cil managed
  {
    .maxstack  8
    ldarg.0
    ldarga.s   'value'
    call       instance string [mscorlib]System.DateTime::ToString()
    call       instance void [System.Windows.Forms]System.Windows.Forms.Control::set_Text(string)
    ret
  }
  .property instance valuetype [mscorlib]System.DateTime Value()
  {
    .get instance valuetype [mscorlib]System.DateTime <NAMESPACE>.<CLASS-NAME>::get_Value()
    .set instance void <NAMESPACE>.<CLASS-NAME>::set_Value(valuetype [mscorlib]System.DateTime)
  }
