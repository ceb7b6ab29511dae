// Asks before a comment is deleted; the server deletes only when the posted confirm_value is "Yes".
function ConfirmCommDel() {
    var form = document.forms[0];
    var input = form.elements["confirm_value"];
    if (!input) {
        input = document.createElement("input");
        input.type = "hidden";
        input.name = "confirm_value";
        form.appendChild(input);
    }
    input.value = confirm("Delete this comment?") ? "Yes" : "No";
}
