// Stand-in for Internet Explorer's ActiveXObject, which no current browser has. The tree's script
// asks it only for "Microsoft.XMLHTTP"; it hands on to the browser's XMLHttpRequest.
function ActiveXObject(progId) {
    return new XMLHttpRequest();
}
