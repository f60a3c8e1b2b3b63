// ShowError(kind, text): shows the text in a box titled by its kind ("Warning", "Info"), with OK.
function ShowError(kind, text) {
    $(function () {
        var box = $('<div class="custom-alert"><div class="custom-alert-title"></div><div class="custom-alert-text"></div>' +
            '<button type="button">OK</button></div>');
        box.find('.custom-alert-title').text(kind);
        box.find('.custom-alert-text').text(text);
        box.find('button').click(function () { box.remove(); });
        $('body').append(box);
        box.find('button').focus();
    });
}
