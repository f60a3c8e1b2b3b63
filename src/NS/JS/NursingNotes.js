// Client side of the Nursing Notes page. The server runs these functions after full and async
// postbacks, some before the form's elements exist: those wait for the document.

// Shows the entry controls when hiddivstat is "1", hides them when "0".
function ShowEntryDiv() {
    $(function () {
        var entry = $('#txtNNDate').add($('#btnTemplatesNotes, #TxtPlanofAction').closest('tr'));
        if ($('#hiddivstat').val() == '1') entry.show(); else entry.hide();
    });
}

// Opens the entry controls and enables Save.
function DisplayNew() {
    $(function () {
        $('#hiddivstat').val('1');
        ShowEntryDiv();
        $('#btSave').prop('disabled', false);
    });
}

// A date picker on Nursing Note Date, which fills it as dd/MM/yyyy hh:mm:ss tt with the time now.
function DrawDatePicker() {
    $(function () {
        $('#txtNNDate').datepicker({
            dateFormat: 'dd/mm/yy',
            onSelect: function (date) {
                var now = new Date(), hours = now.getHours();
                var pad = function (n) { return (n < 10 ? '0' : '') + n; };
                this.value = date + ' ' + pad(hours % 12 || 12) + ':' + pad(now.getMinutes()) + ':' + pad(now.getSeconds()) +
                    (hours < 12 ? ' AM' : ' PM');
            }
        });
    });
}

// Shows the template list.
function NsTemplateNotes() {
    $(function () { $('#DivTemplate').show(); });
}

function ClickSave() {
    $('#btSave').click();
}

$(function () {
    ShowEntryDiv();
    // Alt+S saves also while typing in the note editor.
    CKEDITOR.on('instanceReady', function (e) {
        e.editor.setKeystroke(CKEDITOR.ALT + 83, 'saveNote');
        e.editor.addCommand('saveNote', { exec: ClickSave });
    });
});

// A ticked template's text goes into the note editor ("Notes") or into Plan of Action ("PLAN").
$(document).on('click', '#DivTemplate input[type=checkbox]', function () {
    if (!this.checked) return;
    var text = $(this).closest('td').find('input[id=hidTempDesc]').val();
    if ($('#templatetype').val() == 'Notes') {
        CKEDITOR.instances.txtNursingNotes.insertText(text);
    } else if ($('#templatetype').val() == 'PLAN') {
        $('#TxtPlanofAction').val($('#TxtPlanofAction').val() + text);
    }
});

$(document).on('click', '#btnClose', function () {
    $('#DivTemplate').hide();
});

// "Add New Notes" opens the entry controls for a new note.
$(document).on('click', '#showControlDiv', function (e) {
    e.preventDefault();
    $('#hdnMode, #hidReqNo').val('');
    DisplayNew();
});

// Alt+S saves.
$(document).on('keydown', function (e) {
    if (e.altKey && e.which == 83) { e.preventDefault(); ClickSave(); }
});
