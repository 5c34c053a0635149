# BRIVIREL IO tests (also usable by other parts), loopback only:
#  FTP : pyftpdlib on 127.0.0.1:2121, user ftpuser / ftppass, root /tmp/ftproot (LIST in the
#        MS-DOS style of a Windows FTP server, which IO.DownloadFtpDirectory parses)
#  SFTP: sshd on 127.0.0.1:2222, user sftpuser / sftppass (home /tmp/sftproot, writable by all)
if ! command -v /usr/sbin/sshd >/dev/null || ! /usr/bin/python3 -c 'import pyftpdlib' 2>/dev/null; then
  apt-get install -y -qq openssh-server python3-pyftpdlib >/dev/null 2>&1 ||
    { apt-get update -qq && apt-get install -y -qq openssh-server python3-pyftpdlib >/dev/null; } || true
fi
mkdir -p /tmp/ftproot /tmp/sftproot /tmp/sshd006 /run/sshd && chmod 777 /tmp/ftproot /tmp/sftproot
if ! (exec 3<>/dev/tcp/127.0.0.1/2121) 2>/dev/null; then
  cat > /tmp/ftpserver006.py <<'PY'
import os, time
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import FTPHandler
from pyftpdlib.filesystems import AbstractedFS
from pyftpdlib.servers import FTPServer
class DosFS(AbstractedFS):
    def format_list(self, basedir, listing, ignore_err=True):
        for name in listing:
            try: st = os.stat(os.path.join(basedir, name))
            except OSError: continue
            size = '<DIR>' if os.path.isdir(os.path.join(basedir, name)) else str(st.st_size)
            yield ('%s       %-14s %s\r\n' % (time.strftime('%m-%d-%y  %I:%M%p', time.localtime(st.st_mtime)), size, name)).encode('utf8')
a = DummyAuthorizer(); a.add_user('ftpuser', 'ftppass', '/tmp/ftproot', perm='elradfmwMT')
h = FTPHandler; h.authorizer = a; h.abstracted_fs = DosFS; h.passive_ports = range(30000, 30100)
FTPServer(('127.0.0.1', 2121), h).serve_forever()
PY
  # started in its root: it resolves paths against its working folder, which must outlive the caller's
  (cd /tmp/ftproot && nohup /usr/bin/python3 /tmp/ftpserver006.py >/tmp/ftpserver006.log 2>&1 &)
fi
if ! (exec 3<>/dev/tcp/127.0.0.1/2222) 2>/dev/null; then
  id sftpuser >/dev/null 2>&1 || useradd -d /tmp/sftproot -s /bin/sh sftpuser || true
  echo 'sftpuser:sftppass' | chpasswd || true
  chown sftpuser /tmp/sftproot || true
  [ -f /tmp/sshd006/key ] || ssh-keygen -q -t ed25519 -N '' -f /tmp/sshd006/key || true
  printf '%s\n' 'Port 2222' 'ListenAddress 127.0.0.1' 'HostKey /tmp/sshd006/key' 'PasswordAuthentication yes' \
    'KbdInteractiveAuthentication no' 'UsePAM no' 'PidFile /tmp/sshd006/pid' 'Subsystem sftp internal-sftp' >/tmp/sshd006/config
  /usr/sbin/sshd -f /tmp/sshd006/config -E /tmp/sshd006/log || true
fi
sleep 1
