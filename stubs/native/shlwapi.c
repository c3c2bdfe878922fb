/* Stand-in for shlwapi's PathIsNetworkPathA (declared in clsCommon.vb), built as libshlwapi.so
 * for Mono: a UNC path (\\server\share, or with slashes) is a network path. The program declares
 * the result As Long, so it is returned as 64 bits. */
long long PathIsNetworkPathA(const char *path)
{
    return path && (path[0] == '\\' || path[0] == '/') && path[1] == path[0] && path[2] && path[2] != path[0];
}
