# WebBrowserIntern tests: their stand-in for the desktop's xdg-open fetches the address with curl.
command -v curl >/dev/null || DEBIAN_FRONTEND=noninteractive apt-get install -y curl
