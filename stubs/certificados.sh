#!/usr/bin/env bash
# Stand-in for the certificates installed in the Windows stores: makes two test certificates,
# valid now, and puts each with its private key into Mono's CurrentUser My store. It also creates
# the four stores that NS_Signature.Assinar opens (My and TrustedPeople, CurrentUser and
# LocalMachine). The CurrentUser My store is emptied first, so it holds these two alone.
set -euo pipefail
lojas="$HOME/.config/.mono/certs"
rm -rf "$lojas/My"
mkdir -p "$lojas/My" "$lojas/TrustedPeople" /usr/share/.mono/certs/My /usr/share/.mono/certs/TrustedPeople
tmp=$(mktemp -d)
trap 'rm -rf "$tmp"' EXIT
for cn in "EMPRESA X:11111111000111" "EMPRESA Y:22222222000122"; do
    openssl req -x509 -newkey rsa:2048 -nodes -days 365 -subj "/CN=$cn" \
        -keyout "$tmp/c.key" -out "$tmp/c.pem" 2>/dev/null
    # Mono reads only the older PKCS#12 encryption.
    openssl pkcs12 -export -in "$tmp/c.pem" -inkey "$tmp/c.key" -passout pass:teste \
        -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -out "$tmp/c.pfx"
    openssl x509 -in "$tmp/c.pem" -outform DER -out "$tmp/c.cer"
    certmgr -importKey -c -p teste My "$tmp/c.pfx" >/dev/null
    certmgr -add -c My "$tmp/c.cer" >/dev/null
    openssl x509 -in "$tmp/c.pem" -noout -subject -serial
done
