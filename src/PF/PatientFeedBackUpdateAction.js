// The feedback action page's own script: its messages, the Action-required column, Print, Close
// and View Attachment. The server's scripts call ShowError, ShowSuccess and visibleaction.

function ShowError(title, message) {
    $('<div></div>').text(message).dialog({
        title: title, modal: true,
        buttons: { OK: function () { $(this).dialog('close'); } }
    });
}

function ShowSuccess() {
    ShowError('Success', 'Saved successfully.');
}

// with HideAction=T the server hides the Action text column; this hides the Action-required one
function visibleaction() {
    if ($('#hdnHideAction').val() === 'T') {
        var column = $('#grdOptions th.Right1').index() + 1;
        $('#grdOptions tr > :nth-child(' + column + ')').hide();
    }
}

// the controls stand in the UpdatePanel, which a postback renders anew
$(document).on('click', '#btnPrint', function () { window.print(); });
$(document).on('click', '#CloseButton', function () { window.close(); });
$(document).on('click', '#AttachView', function () { window.open($('#hdnNavigateUrl').val(), '_blank'); });

// ASP.NET AJAX runs pageLoad after every load and postback. Mono's host indents a textarea's text
// with tabs, which the browser would keep as part of it: drop them.
function pageLoad() {
    $('textarea').val(function (i, text) { return text.replace(/^\t+/, ''); });
}
