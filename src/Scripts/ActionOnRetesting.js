// Browser-side functions of the Action on Retesting page: its messages, the two date pickers and
// the result table. The code-behind calls them through RunScript after every postback.

function ShowError(kind, message) {
    alert(kind + ': ' + message);
}

// Dates are written dd/MM/yyyy, the format the code-behind reads. A typed date is left as it is,
// so that the code-behind warns of a bad one.
var datePickerOptions = { timepicker: false, format: 'd/m/Y', validateOnBlur: false };

function FromDatePicker() {
    $('#txtFrmDate').datetimepicker(datePickerOptions);
}

function ToDatePicker() {
    $('#txtToDate').datetimepicker(datePickerOptions);
}

// The result table is the last table of the update panel, which a partial postback replaces. The
// Repeater writes no header row, so the column titles are given here.
function SetDatatable() {
    var titles = ['Sl No', 'Patient No', 'Patient Name', 'Bill No', 'Date', 'Main Procedure', 'Sub Procedure', 'Test',
        'Pre Result', 'Post Result', 'Cancel Reason', 'Corrective Action', 'Preventive Action', 'Save'];
    new DataTable($('#UpdatePanel1 table').last()[0], {
        columns: titles.map(function (title) { return { title: title }; })
    });
}
