# Stand-in for the download server: an HTTP proxy on this machine that answers every
# proxy-form request (GET http://host/path/FILE) with FILE from a folder of sample files.
import functools, http.server, os, sys, urllib.parse


class UpdateHandler(http.server.SimpleHTTPRequestHandler):
    def translate_path(self, path):
        return super().translate_path(os.path.basename(urllib.parse.urlsplit(path).path))


if __name__ == '__main__':
    port = int(sys.argv[1]) if len(sys.argv) > 1 else 8931
    folder = os.path.join(os.path.dirname(os.path.abspath(__file__)), 'updates')
    handler = functools.partial(UpdateHandler, directory=folder)
    http.server.ThreadingHTTPServer(('127.0.0.1', port), handler).serve_forever()
