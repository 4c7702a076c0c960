// The client functions that RadiologyResultCancellation.aspx and its code-behind call.

// Shows a warning, error or info message to the user, titled with its type.
function ShowError(type, message) {
    $('<div></div>').text(message).dialog({ title: type, modal: true, buttons: { OK: function () { $(this).dialog('close'); } } });
}

// The search field's onkeypress: lets digits and control keys through.
function NumbersOnly(event) {
    var key = event.which || event.keyCode;
    return key < 32 || (key >= 48 && key <= 57);
}

function FromDatePicker() {
    $('#txtFromDate').datepicker({ dateFormat: 'dd/mm/yy' });
}

function ToDatePicker() {
    $('#txtToDate').datepicker({ dateFormat: 'dd/mm/yy' });
}

// Sets the rows of the result table apart after each bind.
function SetDatatable() {
    $('tr:has(select[id*=cmbErrType]):odd').css('background-color', '#eef3f8');
}

// Hands the chosen type to the server and enables the search field or the date fields, as the search does for that type.
function SetSearchType(type) {
    $('#hidSearchType').val(type);
    $('#txtSearchType').prop('disabled', type === 'D');
    $('#txtFromDate, #txtToDate').prop('disabled', type !== 'D');
}

$(function () {
    FromDatePicker();
    ToDatePicker();
    SetSearchType($('#hidSearchType').val());
    $(document).on('change', '#cmbSearchType', function () { SetSearchType(this.value); });
});
