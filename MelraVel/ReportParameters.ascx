<%@ Control AutoEventWireup="false" Inherits="MelraVel.ReportParameters" %>
<script type="text/javascript">
// Helpers the generated prompt calls; multiple-value lists post every option they hold.
function addOption(list, value, text) { if (value == "") return; for (var i = 0; i < list.options.length; i++) if (list.options[i].value == value) return; list.options[list.options.length] = new Option(text || value, value); }
function addSelectedValue(from, to) { if (from.selectedIndex >= 0) to.value = from.options[from.selectedIndex].value; }
function moveSelectedOptions(from, to) { for (var i = from.options.length - 1; i >= 0; i--) if (from.options[i].selected) { addOption(to, from.options[i].value, from.options[i].text); from.remove(i); } }
function moveAllOptions(from, to) { for (var i = 0; i < from.options.length; i++) from.options[i].selected = true; moveSelectedOptions(from, to); }
function addCustomValue(input, list) { addOption(list, input.value); input.value = ""; }
function addRangeValues(start, end, list) { addOption(list, start.value + "~" + end.value, "[" + start.value + " .. " + end.value + "]"); }
function selectParameterLists(form) { var s = form.getElementsByTagName("select"); for (var i = 0; i < s.length; i++) if (s[i].multiple && !/Available$/.test(s[i].name)) for (var j = 0; j < s[i].options.length; j++) s[i].options[j].selected = true; }
if (document.forms[0]) document.forms[0].addEventListener("submit", function () { selectParameterLists(this); });
</script>
<div id="ctlParameters" runat="server"></div>
