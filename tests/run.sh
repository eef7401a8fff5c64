#!/usr/bin/env bash
# Builds and runs all tests. The mail test needs an SMTP server on this machine: this script
# installs Debian's python3-aiosmtpd when it is missing, maps the code's host name
# smtp.yourserver.com to 127.0.0.1, starts the server on port 25 with a new Maildir (handed to
# the tests in SF0I_MAILDIR) and stops it afterwards. It needs root.
set -u
cd "$(dirname "$0")/.."
if ! /usr/bin/python3 -c "import aiosmtpd" 2>/dev/null; then
  apt-get update && apt-get install -y python3-aiosmtpd || exit 1
fi
grep -q "^127\.0\.0\.1[[:space:]]\+smtp\.yourserver\.com\b" /etc/hosts || echo "127.0.0.1 smtp.yourserver.com" >> /etc/hosts
export SF0I_MAILDIR="$(mktemp -d)/maildir"
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox "$SF0I_MAILDIR" &
server=$!
for _ in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/25) 2>/dev/null && break; sleep 0.1; done
dotnet test tests
code=$?
kill "$server"
exit $code
