// Small functions the pages' scripts call (loaded by the master pages, after jQuery and jQuery UI).

// '{0} of {1}'.format(a, b)
String.prototype.format = function () {
    var args = arguments;
    return this.replace(/\{(\d+)\}/g, function (m, i) { return typeof args[i] === 'undefined' ? m : args[i]; });
};

// A size in bytes as text in B, KB, MB or GB.
function formatFileSize(bytes) {
    var units = ['B', 'KB', 'MB', 'GB'], i = 0;
    while (bytes >= 1024 && i < units.length - 1) { bytes /= 1024; i++; }
    return (i === 0 ? bytes : bytes.toFixed(2)) + ' ' + units[i];
}

// The message (HTML) in a jQuery UI dialog, titled Information when isOK, else Error; it closes by
// itself after closeAfterSeconds when that is above 0 (as HelpersObnorelPublic.Notification.DialogBox).
function akDialogShow(message, isOK, closeAfterSeconds) {
    var d = $('<div></div>').html(message).appendTo('body').dialog({
        modal: true, title: isOK ? 'Information' : 'Error',
        buttons: { OK: function () { $(this).dialog('close'); } },
        close: function () { $(this).dialog('destroy').remove(); }
    });
    if (closeAfterSeconds > 0) setTimeout(function () { if (d.dialog('instance')) d.dialog('close'); }, closeAfterSeconds * 1000);
}

// The editor's pop-up window: url in a jQuery UI dialog titled title (HTML), width and height in pixels
// (null: nearly the whole window). Closing it rebinds the grid given (a jQuery object of a RadGrid), if any.
function radWin_Open(url, title, width, height, grid) {
    var d = $('<div style="padding:0;overflow:hidden"><iframe style="border:0;width:100%;height:100%"></iframe></div>').appendTo('body');
    d.dialog({
        modal: true, width: width || $(window).width() - 60, height: height || $(window).height() - 60,
        close: function () {
            $(this).dialog('destroy').remove();
            if (grid && grid.length) $find(grid.attr('id')).get_masterTableView().rebind();
        }
    });
    d.parent().find('.ui-dialog-title').html(title);
    d.find('iframe').attr('src', url);
}
