// Stand-in for Internet Explorer's ActiveXObject, for other browsers. The tree's script (ob_tm) creates
// "Microsoft.XMLHTTP" to load child nodes; this answers it with the browser's own XMLHttpRequest.
function ActiveXObject(progId) {
    if (progId != "Microsoft.XMLHTTP") throw new Error("ActiveXObject: " + progId + " is not available here");
    return new XMLHttpRequest();
}
